' Holds a filled area made of one outer polygon (Points) and zero or more inner polygons
' (ChildPoints) cut out of it as holes, and converts it to and from WPF geometry. ChildPoints and
' ChildPointCount are kept together: every loop over the holes runs to ChildPointCount, so the
' array must hold at least that many entries. ToMediaGeometry subtracts each hole from the outline
' in array order. The shared FromMediaGeometry goes the other way: it flattens any geometry to
' closed polylines and groups them into one SdoRegion per outline, each with its holes. The copy
' constructor, Clone, Offset and IsEquals treat the outline and every hole alike.
Imports System.Collections.Generic
Imports System.Windows.Media

''' <summary>
''' 幅付き線図形領域オブジェクト
''' </summary>
<Serializable()> _
Public Class SdoRegion

#Region "メンバー変数定義"
    ''' <summary>
    ''' 輪郭座標列
    ''' </summary>
    ''' <remarks></remarks>
    Public Points As SdoPointCollection = Nothing

    ''' <summary>
    ''' 輪郭内の除去する座標列郡定義
    ''' </summary>
    ''' <remarks></remarks>
    Public ChildPoints() As SdoPointCollection = Nothing

    ''' <summary>
    ''' 輪郭内の除去する座標列の数を取得
    ''' </summary>
    Public ChildPointCount As Integer = 0

    ''' <summary>
    ''' 面積を取得
    ''' </summary>
    Public ReadOnly Property Area() As Double
        Get
            ' The outline's absolute polygon area is the starting value, so the winding direction
            ' of a polygon never changes the sign of its contribution.
            Dim value As Double = _
                Math.Abs(SdoTools.GetPolygonArea(Me.Points))
            Dim index As Integer
            For index = 0 To Me.ChildPointCount - 1
                ' Each hole's absolute area is subtracted, so a hole always reduces the result
                ' whatever its winding.
                value -= Math.Abs(SdoTools.GetPolygonArea(Me.ChildPoints(index)))
            Next
            ' The sum is divided by 1000 squared. For example, a 2000 × 1000 outline with a 500 ×
            ' 500 hole gives (2,000,000 − 250,000) / 1,000,000 = 1.75. With coordinates in
            ' millimetres, as Offset's parameters are described, that is square metres.
            value /= Math.Pow(1000, 2)

            Return value
        End Get
    End Property
#End Region

#Region "クラスインスタンス作成処理"
    ''' <summary>
    ''' インススタンス作成処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' A new region has an empty outline collection and no holes.
        MyBase.New()

        Me.Points = New SdoPointCollection
        ' ReDim to -1 leaves an empty array rather than Nothing, which matches ChildPointCount =
        ' 0.
        ReDim Me.ChildPoints(-1)
        Me.ChildPointCount = 0
    End Sub
    ''' <summary>
    ''' 複製によるインスタンス作成処理
    ''' </summary>
    ''' <param name="sourceRegion">
    ''' 複製元クラスのインスタンス
    ''' </param>
    ''' <remarks>
    ''' 複製元クラスのデータをコピーします
    ''' </remarks>
    Public Sub New(ByVal sourceRegion As SdoRegion)
        ' Delegates to the three-argument constructor, which builds new SdoPointCollection objects
        ' from the source outline and from each hole, so the copy holds none of sourceRegion's
        ' collection instances.
        Me.New(sourceRegion.Points, _
               sourceRegion.ChildPoints, _
               sourceRegion.ChildPointCount)
    End Sub
    ''' <summary>
    ''' インススタンス作成処理
    ''' </summary>
    ''' <param name="outlinePoints">輪郭座標列</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal outlinePoints As SdoPointCollection)
        ' An outline-only region: with a hole count of 0, the Nothing array is never read.
        Me.New(outlinePoints, _
               Nothing, _
               0)
    End Sub
    ''' <summary>
    ''' インススタンス作成処理
    ''' </summary>
    ''' <param name="outlinePoints">輪郭座標列</param>
    ''' <param name="childPoints">輪郭内の除去する座標列群</param>
    ''' <param name="childPointCount">輪郭内の除去する座標列数
    ''' </param>
    ''' <remarks></remarks>
    Public Sub New(ByVal outlinePoints As SdoPointCollection, _
                   ByVal childPoints() As SdoPointCollection, _
                   ByVal childPointCount As Integer)
        MyBase.New()

        ' The outline is always a new collection built from outlinePoints, never the instance
        ' passed in.
        Me.Points = _
            New SdoPointCollection(outlinePoints)

        ' The hole loop is driven by childPointCount, not by the array length. Entries past
        ' childPointCount are ignored, and a non-Nothing childPoints must hold at least
        ' childPointCount entries.
        If childPointCount = 0 Then
            ReDim Me.ChildPoints(-1)
        Else
            Dim listChildPoints As New List(Of SdoPointCollection)
            Dim index As Integer
            For index = 0 To childPointCount - 1
                ' When childPoints is Nothing but the count is positive, for example 2, the region
                ' gets two empty hole collections.
                If Not (childPoints Is Nothing) Then
                    listChildPoints.Add( _
                            New SdoPointCollection(childPoints(index)))
                Else
                    listChildPoints.Add( _
                            New SdoPointCollection())
                End If
            Next
            Me.ChildPoints = listChildPoints.ToArray
        End If
        ' The count is stored as given, including 0, so it always matches the length of the array
        ' built above.
        Me.ChildPointCount = childPointCount
    End Sub

#End Region

#Region "メンバー処理"
    ''' <summary>
    ''' このインスタンスの複製インスタンスを作成する
    ''' </summary>
    ''' <returns>複製インスタンス</returns>
    ''' <remarks></remarks>
    Public Function Clone() As SdoRegion
        ' Me.ChildPoints.Clone is a shallow copy of the array. The constructor builds new
        ' collections from its entries, and the loop below then replaces each hole of the result
        ' with that hole's own Clone.
        Dim result As New SdoRegion( _
                Me.Points.Clone, _
                Me.ChildPoints.Clone, _
                Me.ChildPointCount)

        Dim index As Integer
        For index = 0 To result.ChildPointCount - 1
            result.ChildPoints(index) = _
                result.ChildPoints(index).Clone
        Next

        Return result
    End Function
    ''' <summary>
    ''' 図形オブジェクト移動処理
    ''' </summary>
    ''' <param name="dp">移動量</param>
    ''' <remarks></remarks>
    Public Sub Offset(ByRef dp As SdoPoint)
        ' Only dp.X and dp.Y are read, so the caller's point is not changed despite ByRef.
        Me.Offset(dp.X, dp.Y)
    End Sub
    ''' <summary>
    ''' 図形オブジェクト移動処理
    ''' </summary>
    ''' <param name="dx">X軸移動量(ミリメートル）</param>
    ''' <param name="dy">Y軸移動量(ミリメートル）</param>
    ''' <remarks></remarks>
    Public Sub Offset(ByVal dx As Double, _
                      ByVal dy As Double)
        '-- 輪郭座標列を移動させる
        Me.Points.Offset(dx, dy)
        Dim index As Integer
        ' Each hole moves by the same amount as the outline, so it keeps its position inside it.
        For index = 0 To Me.ChildPointCount - 1
            '-- 輪郭内の除去する座標列郡を移動させる
            Me.ChildPoints(index).Offset(dx, dy)
        Next
    End Sub
    ''' <summary>
    ''' 等価検査処理
    ''' </summary>
    ''' <param name="source">検査インスタンス</param>
    ''' <returns>判定結果</returns>
    ''' <remarks>
    ''' True=等価
    ''' False=非等価
    ''' </remarks>
    Public Function IsEquals(ByVal source As SdoRegion) As Boolean
        Dim result As Boolean = False

        ' Nothing is never equal. The outline is compared first, and the holes only when both
        ' regions have the same count.
        If Not (source Is Nothing) Then
            If Me.Points.IsEquals(source.Points) Then
                If Me.ChildPointCount = source.ChildPointCount Then
                    result = True
                    Dim index As Integer
                    ' Holes are compared pairwise by index, so the same holes in a different order
                    ' make the regions unequal. The loop stops at the first mismatch.
                    For index = 0 To Me.ChildPointCount - 1
                        If Not (Me.ChildPoints(index).IsEquals( _
                                source.ChildPoints(index))) Then
                            '-- 不等価を検出した時は処理を抜ける
                            result = False
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        Return result
    End Function
    ''' <summary>
    ''' 幅付き線図形領域を包含する矩形領域情報の作成処理
    ''' </summary>
    ''' <returns>矩形領域を表すインスタンス</returns>
    ''' <remarks></remarks>
    Public Function GetRectRegion() As SdoRectRegion
        ' The bounding rectangle comes from the outline alone; holes are not consulted.
        If Not (Me.Points Is Nothing) Then
            Return Me.Points.GetRectRegion()
        Else
            ' With no outline, an all-zero rectangle is returned instead of Nothing.
            Return New SdoRectRegion(0, 0, 0, 0)
        End If
    End Function

    ''' <summary>
    ''' 幅付き線図形領域のWPF幾何オブジェクト作成処理
    ''' </summary>
    Public Function ToMediaGeometry() As System.Windows.Media.Geometry
        ' isRound defaults to False.
        Return Me.ToMediaGeometry(False)
    End Function
    ''' <summary>
    ''' 幅付き線図形領域のWPF幾何オブジェクト作成処理
    ''' </summary>
    ''' <param name="isRound">円として扱うか？</param>
    ''' <returns>作成したWPF用幾何オブジェクトを返す</returns>
    ''' <remarks>
    ''' "True"を指定すると円として扱います
    ''' </remarks>
    Public Function ToMediaGeometry(ByVal isRound As Boolean) As System.Windows.Media.Geometry
        '--- 戻り値作成
        Dim result As System.Windows.Media.Geometry = Nothing

        ' With no outline, or when the outline yields no geometry, Nothing is returned and the
        ' holes are ignored.
        If Not (Me.Points Is Nothing) Then
            '--- 外形線座標情報の追加
            result = Me.Points.ToMediaGeometry(True, _
                                               isRound)

            If Not (result Is Nothing) Then
                '--- 自身の要素を作成
                Dim index As Integer
                For index = 0 To Me.ChildPointCount - 1
                    '--- 内部座標群データの結合
                    Dim geoPoints _
                        As System.Windows.Media.Geometry = _
                        Me.ChildPoints(index).ToMediaGeometry( _
                                                          True, _
                                                          isRound)
                    If Not (geoPoints Is Nothing) Then
                        ' Each hole wraps the previous result in a new Exclude CombinedGeometry,
                        ' so after two holes the result is (outline − hole1) − hole2. A hole whose
                        ' geometry is Nothing is skipped.
                        result = New System.Windows.Media.CombinedGeometry( _
                                        System.Windows.Media.GeometryCombineMode.Exclude, _
                                        result, _
                                        geoPoints)
                    End If
                Next

                ' Freezing makes the finished geometry unmodifiable and usable from other threads.
                ' CanFreeze is checked first because Freeze throws when the object cannot be
                ' frozen.
                If result.CanFreeze Then
                    result.Freeze()
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' 幅付き線図形領域のWPF幾何オブジェクトから
    ''' 幅付き線図形領域データ作成処理
    ''' </summary>
    ''' <param name="geometry">幾何オブジェクト</param>
    ''' <returns>幅付き線図形領域インスタンス</returns>
    ''' <remarks></remarks>
    Public Shared Function FromMediaGeometry( _
                    ByVal geometry As System.Windows.Media.Geometry) _
           As SdoRegion()
        ' isRound is False here, matching the default of ToMediaGeometry().
        Return SdoRegion.FromMediaGeometry(geometry, False)
    End Function
    ''' <summary>
    ''' 幅付き線図形領域のWPF幾何オブジェクトから
    ''' 幅付き線図形領域データ作成処理
    ''' </summary>
    ''' <param name="geometry">幾何オブジェクト</param>
    ''' <param name="isRound">円として扱うか？</param>
    ''' <returns>幅付き線図形領域インスタンス</returns>
    ''' <remarks></remarks>
    Public Shared Function FromMediaGeometry( _
                    ByVal geometry As System.Windows.Media.Geometry, _
                    ByVal isRound As Boolean) _
           As SdoRegion()

        '--- 戻り値作成
        Dim result As New List(Of SdoRegion)

        ' A Nothing geometry, or one whose outlined path has no usable figures, yields an empty
        ' array rather than Nothing.
        If Not (geometry Is Nothing) Then
            '--- 図形線図形領域座標を取得するクラスインスタンスの作成
            Dim listPoints As New List(Of SdoPointCollection)

            '--- デバイス座標系での線図形データ取得
            Dim pathGeometry As System.Windows.Media.PathGeometry = _
                    geometry.GetOutlinedPathGeometry()

            If Not (pathGeometry Is Nothing) Then
                '-- (1) WPFフィグラム -> 2次元座標点列群に変換する
                Dim items As New List(Of PathGeometry)
                Dim figure As PathFigure
                For Each figure In pathGeometry.Figures
                    ' Only closed figures with at least one non-empty PolyLineSegment are kept,
                    ' because the conversion below reads nothing but polyline points.
                    If figure.IsClosed Then
                        Dim isAdd As Boolean = False
                        Dim seg As PathSegment
                        For Each seg In figure.Segments
                            Dim segLine As PolyLineSegment = _
                                    TryCast(seg, PolyLineSegment)
                            If Not (segLine Is Nothing) Then
                                If Not (segLine.Points.Count = 0) Then
                                    isAdd = True
                                    Exit For
                                End If
                            End If
                        Next

                        If isAdd Then
                            Dim newItem As New PathGeometry
                            ' Each kept figure gets its own PathGeometry, so that
                            ' FillContainsWithDetail can test one figure against another. Nonzero
                            ' fill counts the figure's whole interior as filled.
                            newItem.FillRule = FillRule.Nonzero
                            newItem.Figures.Add(figure)

                            items.Add(newItem)
                        End If
                    End If
                Next

                '-- (2) 子内部領域が親内部領域に含まれている場合に処理
                Do While items.Count <> 0
                    ' Each pass builds one region. newChildItems holds the outline at index 0 and
                    ' its holes after it, and newOutlineItems collects figures disjoint from
                    ' items(0) for later passes. Example: [A, C, B] with C inside A and B apart
                    ' gives A with hole C, then B on its own.
                    Dim newOutlineItems As List(Of PathGeometry) = Nothing
                    Dim newChildItems As New List(Of PathGeometry)

                    '-- 親内部領域の線幅オフセット外形線を追加
                    newChildItems.Add(items(0))

                    Dim subItem As Integer
                    For subItem = 1 To items.Count - 1
                        ' items(0).FillContainsWithDetail(x) describes x relative to items(0):
                        ' Empty means no overlap, and FullyContains means x lies wholly inside
                        ' items(0).
                        Select Case items(0).FillContainsWithDetail(items(subItem))
                            Case IntersectionDetail.Empty
                                If newOutlineItems Is Nothing Then
                                    newOutlineItems = New List(Of PathGeometry)
                                End If
                                ' Disjoint figures are deferred, and may form a region of their
                                ' own in a later pass.
                                newOutlineItems.Add(items(subItem))

                            ' items(0) lies inside this figure, or the two cross: the figure becomes the
                            ' outline when it is the largest so far.
                            Case IntersectionDetail.Intersects, IntersectionDetail.FullyInside
                                ' Example: items [C, A] with C inside A gives FullyInside; A has
                                ' the larger area, so it moves to index 0 as the outline and C
                                ' becomes a hole.
                                If items(subItem).GetArea() > _
                                   newChildItems(0).GetArea() Then
                                    newChildItems.Insert(0, items(subItem))
                                Else
                                    newChildItems.Add(items(subItem))
                                End If

                            Case IntersectionDetail.FullyContains
                                ' A figure wholly inside the current candidate becomes a hole of
                                ' this region.
                                newChildItems.Add(items(subItem))

                            Case Else

                        End Select
                    Next

                    ' When nothing was deferred, every remaining figure belongs to this region and
                    ' the loop ends after it.
                    If newOutlineItems Is Nothing Then
                        items.Clear()
                    Else
                        ' If a larger figure replaced items(0) as outline, the deferred figures
                        ' were tested only against the old one, so each is tested again against
                        ' the new outline. Intersecting ones join this region, with the larger
                        ' becoming the outline; contained ones become holes; the rest return to
                        ' items.
                        If Not (newChildItems(0) Is items(0)) Then
                            items.Clear()

                            Dim index2 As Integer
                            For index2 = 0 To newOutlineItems.Count - 1
                                Select Case newChildItems(0).FillContainsWithDetail(newOutlineItems(index2))
                                    Case IntersectionDetail.Intersects
                                        If newOutlineItems(index2).GetArea() > _
                                           newChildItems(0).GetArea() Then
                                            newChildItems.Insert(0, newOutlineItems(index2))
                                        Else
                                            newChildItems.Add(newOutlineItems(index2))
                                        End If

                                    Case IntersectionDetail.FullyContains
                                        newChildItems.Add(newOutlineItems(index2))

                                    Case Else
                                        items.Add(newOutlineItems(index2))
                                End Select
                            Next

                        Else
                            ' Otherwise the deferred figures become the work list. items(0) and
                            ' everything assigned to this region drop out, so the list shrinks on
                            ' every pass and the loop ends.
                            items = newOutlineItems
                        End If
                    End If

                    Dim newData As New SdoRegion()
                    Dim listNewChildPoints As List(Of SdoPointCollection) = Nothing
                    Dim pathIndex As Integer
                    For pathIndex = 0 To newChildItems.Count - 1
                        Dim path As PathFigure
                        For Each path In newChildItems(pathIndex).Figures
                            Dim seg As PathSegment
                            For Each seg In path.Segments
                                Dim segLine As PolyLineSegment = _
                                        TryCast(seg, PolyLineSegment)
                                If Not (segLine Is Nothing) Then
                                    ' Only the first non-empty PolyLineSegment of each figure is
                                    ' converted. The Exit For below leaves the segment loop, not
                                    ' the figure loop.
                                    If Not (segLine.Points.Count = 0) Then

                                        ' The figure at index 0 fills the outline collection that
                                        ' New SdoRegion() created, and every later figure becomes
                                        ' a hole.
                                        If pathIndex = 0 Then
                                            '-- 親の内部領域の時は処理
                                            newData.Points.Import( _
                                                    New SdoPointCollection(segLine.Points, isRound))

                                        Else
                                            '-- 子の内部領域の時は処理
                                            If listNewChildPoints Is Nothing Then
                                                listNewChildPoints = New List(Of SdoPointCollection)
                                            End If
                                            listNewChildPoints.Add(New SdoPointCollection(segLine.Points, isRound))
                                        End If

                                        '-- 1つ目の線分を作成したら終了
                                        Exit For
                                    End If
                                End If
                            Next
                        Next
                    Next

                    ' ChildPointCount and ChildPoints are set together, so every loop bounded by
                    ' the count finds an entry. A region with no holes keeps the empty array from
                    ' its constructor.
                    If Not (listNewChildPoints Is Nothing) Then
                        '-- 作成されたデータが存在する場合はデータバッファーに追加
                        newData.ChildPointCount = listNewChildPoints.Count
                        newData.ChildPoints = listNewChildPoints.ToArray
                    End If

                    '-- データを追加
                    result.Add(newData)
                Loop
            End If
        End If

        ' The result has one region per pass of the loop, in the order the outlines were found.
        Return result.ToArray
    End Function
#End Region

End Class
