''' <summary>領域</summary>
<Serializable()> _
Public Class SdoRegionShape

    Inherits SdoShape

    ''' <summary>SdoRegionShape クラスの新しいインスタンスを初期化します。</summary>
    ''' <param name="ownerCollection">所属する図形コレクション</param>
    ''' <param name="key">キー値</param>
    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        MyBase.New(ownerCollection, key, layerKey)

        '   新規図形は必ず多角形終了なので、Nothingで初期化されている明示的にTrueを設定
        Me.Closed = True

        ' A new region has no outline and is filled with blue at alpha 128, so it is half
        ' transparent.
        Me.LineDraw = False
        Me.FillDraw = True
        Me.FillColor = Color.FromArgb(128, Color.Blue)
    End Sub

    ''' <summary>(固定値) 図形タイプを返します。</summary>
    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.領域
        End Get
    End Property

    ''' <summary>(固定値) 図形次元を返します。</summary>
    Public Overrides ReadOnly Property ShapeDimension() As SdoShapeDimensions
        Get
            Return SdoShapeDimensions.次元1
        End Get
    End Property

    ''' <summary>図形選択の描画を行います。</summary>
    ''' <param name="d">図形選択描画パラメータ</param>
    ''' <remarks>枠を薄く塗潰して表す</remarks>
    Public Overrides Sub DrawSelection(ByVal d As SdoShapeSelectionDrawArgs)
        ' Selection is shown by filling the region with the selection brush. With no work points
        ' nothing is drawn, and the region is disposed after use.
        If WorkDatas.Count > 0 Then
            With d.Device
                Dim region As Region = CreateFillRegion(d.Device)

                If region IsNot Nothing Then
                    .Graph.FillRegion(d.RegionBrush, region)

                    region.Dispose()
                    region = Nothing
                End If
            End With
        End If
    End Sub

    ''' <summary>図形のオーナー コントロールから新しい位置に編集ハンドルを移動する際の線を描画します。</summary>
    ''' <param name="d">描画パラメータ</param>
    ''' <param name="editHandle">移動する編集ハンドル</param>
    ''' <param name="offsetX">Xオフセット値</param>
    ''' <param name="offsetY">Yオフセット値</param>
    ''' <remarks>領域には終点指定ドラッグ無し</remarks>
    Public Overrides Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, ByVal offsetX As Double, ByVal offsetY As Double)
        ' Every handle drag previews as a move of the whole region.
        DrawMoving(d, offsetX, offsetY)
    End Sub

    ''' <summary>必要なデータを更新します。</summary>
    Protected Overrides Sub RefreshBefore()
        ' The outer ring and the child rings are copied into the work data. The child array is
        ' resized to the length of VertexesChilds, missing entries are created, and each entry is
        ' imported. The child count is copied separately from VertexesChildCount, and that count
        ' is what CompareRegion loops over.
        WorkDatas.Import(Me.Vertexes)
        WorkDataChildCount = VertexesChildCount
        Array.Resize(WorkDataChilds, VertexesChilds.Length)
        For i As Integer = 0 To WorkDataChilds.Length - 1
            If WorkDataChilds(i) Is Nothing Then
                WorkDataChilds(i) = New SdoPointCollection
            End If
            WorkDataChilds(i).Import(VertexesChilds(i))
        Next

        ' Unless the pin type is Custom, the pin is the centre of the outer ring's bounding
        ' rectangle.
        If _pinType <> SdoShapePinTypes.Custom Then
            _pin = WorkDatas.GetRectRegion().Center
        End If
    End Sub

    ''' <summary>指定した頂点コレクションとカレント図形の頂点コレクションの図形が同じか比較します。</summary>
    ''' <param name="regionPoints">頂点コレクション</param>
    ''' <param name="regionChildPoints">子頂点コレクション</param>
    ''' <param name="regionChildPointCount">子頂点コレクションの数</param>
    Public Function CompareRegion(ByVal regionPoints As SdoPointCollection, _
                                  ByVal regionChildPoints As SdoPointCollection(), _
                                  ByVal regionChildPointCount As Integer) _
                              As Boolean
        '   初期値は図形が違うとする
        Dim resultCompareOK As Boolean = False

        ' The outer rings must match by ShiftCompare, and the child counts must be equal, before
        ' any child is checked.
        If WorkDatas.ShiftCompare(regionPoints) Then

            '   子頂点コレクションの数を比較する
            If regionChildPointCount = WorkDataChildCount Then
                '   初期値は一致にしておく（この後の子ループで不一致を考慮するため）
                resultCompareOK = True

                '   子要素でループ
                Dim dic As New Dictionary(Of Integer, String)

                ' Each own child must find a given child, not yet matched, that ShiftCompares
                ' equal. dic is used only for its keys, the given indexes already matched, so each
                ' given child pairs with at most one own child. After child i, dic must hold i+1
                ' entries; otherwise no partner was found and the result is False. Example: own A,
                ' B against given B', A' matches A to index 1 and B to index 0, giving True. With
                ' zero children, the outer match alone decides.
                For i As Integer = 0 To Me.WorkDataChildCount - 1
                    For areaIndex As Integer = 0 To regionChildPointCount - 1
                        If dic.ContainsKey(areaIndex) = False Then
                            If Me.WorkDataChilds(i).ShiftCompare(regionChildPoints(areaIndex)) Then
                                dic.Add(areaIndex, Nothing)

                                Exit For
                            End If
                        End If
                    Next

                    If i <> dic.Count - 1 Then
                        resultCompareOK = False

                        Exit For
                    End If
                Next
            End If
        End If

        Return resultCompareOK
    End Function

End Class
