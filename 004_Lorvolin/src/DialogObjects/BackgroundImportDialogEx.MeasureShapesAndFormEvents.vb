' Keeps a pair of measuring bars on the dialog's drawing page in step with a grid of background
' adjustment values. It creates, restores and deletes those bars and their layer while recording
' each change in an undo buffer, and it applies width and height scaling to background shapes. A
' bar is recognised by a MeasureShapeTag on a group shape and counts as in use only while its
' layer is visible; the refresh routine copies bar geometry into a BackgroundAdjustValue and
' reloads the grid only when a measured size changed. The layer restore returns a key that the
' shape restore needs, so the layer has to exist before a bar is copied onto it. The form events
' set up the grid and context menu on load, restore dock settings and attach page handlers when
' shown, ask about unsaved edits on a user close, and release the page, root and handlers when
' closed.
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Namespace DialogObjects

    Partial Public Class BackgroundImportDialogEx
        Inherits Form

        'ドキュメント

        ''' <summary>
        ''' UI情報をもとに、計測シェイプの状態を更新する
        ''' </summary>
        ''' <param name="adjustValue">UI情報</param>
        Private Sub RefreshBackgroundAdjustUI(adjustValue As BackgroundAdjustValue)
            '各方向の幅をグリッドに反映させる
            Dim w As Double = 0
            Dim h As Double = 0
            ' Either bar being visible is enough here; a hidden bar leaves its measure at 0 and
            ' its stored info untouched, so with only the X bar visible WidthMeasure becomes that
            ' bar's width, HeightMeasure becomes 0 and YMeasureShapeInfo keeps whatever it held
            ' before.
            If Me.IsMeasureShapeUseState(_xMeasureShapeKey) OrElse Me.IsMeasureShapeUseState(_yMeasureShapeKey) Then
                '計測シェイプが表示中⇒大きさを反映

                'シェイプが使える(＝レイヤーが表示)状態のはずなので、シェイプは取得できるはず。
                Dim xMeasureShape As SdoGroupShape = Nothing
                Dim yMeasureShape As SdoGroupShape = Nothing
                If Me.IsMeasureShapeUseState(_xMeasureShapeKey) Then
                    ' DirectCast is used because IsMeasureShapeUseState has already found a tagged
                    ' group shape at this key; the info object is created on first use and
                    ' afterwards overwritten in place with the bar's pin type, pin, size and
                    ' angle.
                    xMeasureShape = DirectCast(_sdoActivePage.Shapes.Item(_xMeasureShapeKey), SdoGroupShape)
                    w = xMeasureShape.Width
                    If adjustValue.XMeasureShapeInfo Is Nothing Then adjustValue.XMeasureShapeInfo = New BackgroundAdjustValue.MeasureShapeInfo()
                    With adjustValue.XMeasureShapeInfo
                        .PinType = xMeasureShape.PinType
                        .Pin = xMeasureShape.Pin
                        .Width = xMeasureShape.Width
                        .Height = xMeasureShape.Height
                        .Angle = xMeasureShape.Angle
                    End With
                End If
                If Me.IsMeasureShapeUseState(_yMeasureShapeKey) Then
                    yMeasureShape = DirectCast(_sdoActivePage.Shapes.Item(_yMeasureShapeKey), SdoGroupShape)
                    ' Only the Y bar's height feeds the measure, as only the X bar's width does
                    ' above, but the full geometry of each bar is stored.
                    h = yMeasureShape.Height
                    If adjustValue.YMeasureShapeInfo Is Nothing Then adjustValue.YMeasureShapeInfo = New BackgroundAdjustValue.MeasureShapeInfo()
                    With adjustValue.YMeasureShapeInfo
                        .PinType = yMeasureShape.PinType
                        .Pin = yMeasureShape.Pin
                        .Width = yMeasureShape.Width
                        .Height = yMeasureShape.Height
                        .Angle = yMeasureShape.Angle
                    End With
                End If
            Else
                '計測シェイプが非表示中⇒大きさをreset
                If Me.IsBackgroundShape(_sdoActivePage, LayerOwnerDatas.BackgroundPicture) Then
                    '背景レイヤ（図面）があればー⇒表記変更（背景レイヤ0レベルなしみたいな？）
                    w = -2
                    h = -2
                Else
                    '背景レイヤもない場合
                    w = -1
                    h = -1
                End If
                adjustValue.XMeasureShapeInfo = Nothing
                adjustValue.YMeasureShapeInfo = Nothing
            End If

            ' LoadBackgroundAdjustValue runs only when WidthMeasure or HeightMeasure actually
            ' changes; a bar that is moved or rotated without resizing updates its stored info but
            ' triggers no reload.
            Dim modified As Boolean = False
            If adjustValue.WidthMeasure <> w Then
                adjustValue.WidthMeasure = w
                modified = True
            End If
            If adjustValue.HeightMeasure <> h Then
                adjustValue.HeightMeasure = h
                modified = True
            End If

            If modified Then
                Me.LoadBackgroundAdjustValue(adjustValue)
            End If
        End Sub


        ''' <summary>
        ''' Follows the same flow as RefreshBackgroundAdjustUI except that both bars must be visible
        ''' (AndAlso) before any geometry is read; if either one is hidden, both measures fall to
        ''' the -1 or -2 sentinel and both stored infos are cleared.
        ''' </summary>
        Private Sub RefreshBackgroundAdjustUI_Original(adjustValue As BackgroundAdjustValue)
            Dim w As Double = 0
            Dim h As Double = 0
            If Me.IsMeasureShapeUseState(_xMeasureShapeKey) AndAlso Me.IsMeasureShapeUseState(_yMeasureShapeKey) Then
                '計測シェイプが表示中⇒大きさを反映
                'シェイプが使える(＝レイヤーが表示)状態のはずなので、シェイプは取得できるはず。
                Dim xMeasureShape = DirectCast(_sdoActivePage.Shapes.Item(_xMeasureShapeKey), SdoGroupShape)
                Dim yMeasureShape = DirectCast(_sdoActivePage.Shapes.Item(_yMeasureShapeKey), SdoGroupShape)
                w = xMeasureShape.Width
                h = yMeasureShape.Height

                If adjustValue.XMeasureShapeInfo Is Nothing Then adjustValue.XMeasureShapeInfo = New BackgroundAdjustValue.MeasureShapeInfo()
                With adjustValue.XMeasureShapeInfo
                    .PinType = xMeasureShape.PinType
                    .Pin = xMeasureShape.Pin
                    .Width = xMeasureShape.Width
                    .Height = xMeasureShape.Height
                    .Angle = xMeasureShape.Angle
                End With

                If adjustValue.YMeasureShapeInfo Is Nothing Then adjustValue.YMeasureShapeInfo = New BackgroundAdjustValue.MeasureShapeInfo()
                With adjustValue.YMeasureShapeInfo
                    .PinType = yMeasureShape.PinType
                    .Pin = yMeasureShape.Pin
                    .Width = yMeasureShape.Width
                    .Height = yMeasureShape.Height
                    .Angle = yMeasureShape.Angle
                End With
            Else
                '計測シェイプが非表示中⇒大きさをreset
                If Me.IsBackgroundShape(_sdoActivePage, LayerOwnerDatas.BackgroundPicture) Then
                    '背景レイヤ（図面）があればー⇒表記変更（背景レイヤ0レベルなしみたいな？）
                    w = -2
                    h = -2
                Else
                    '背景レイヤもない場合
                    w = -1
                    h = -1
                End If
                adjustValue.XMeasureShapeInfo = Nothing
                adjustValue.YMeasureShapeInfo = Nothing
            End If

            Dim modified As Boolean = False
            If adjustValue.WidthMeasure <> w Then adjustValue.WidthMeasure = w : modified = True
            If adjustValue.HeightMeasure <> h Then adjustValue.HeightMeasure = h : modified = True

            If modified Then Me.LoadBackgroundAdjustValue(adjustValue)
        End Sub


        ''' <summary>
        ''' 計測シェイプが使用されているかどうか
        ''' </summary>
        ''' <param name="measureShapeKey">計測シェイプのキー</param>
        ''' <returns>使用中の場合true、それ以外の場合false</returns>
        Private Function IsMeasureShapeUseState(ByVal measureShapeKey As Integer) As Boolean
            ' Returns True only when GetMeasureShape finds a tagged group shape at the key and
            ' that shape's layer is visible; a missing key, an untagged shape or a hidden layer
            ' each give False.
            Dim result = False
            '計測対応のシェイプがあるか
            Dim sdoShape = Me.GetMeasureShape(measureShapeKey)
            If sdoShape IsNot Nothing Then
                If sdoShape.Layer.Visible Then
                    result = True       'レイヤーが見える状態
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' 計測レイヤーの取得
        ''' </summary>
        ''' <param name="measureLayerKey">計測レイヤーのKey</param>
        ''' <returns>計測レイヤー（取得できなかったらNothing）</returns>
        Private Function GetMeasureLayer(ByVal measureLayerKey As Integer) As SdoLayer
            Dim result As SdoLayer = Nothing

            ' Contains is checked first so an absent key yields Nothing instead of reaching Item.
            If _sdoActivePage.Layers.Contains(measureLayerKey) Then
                result = _sdoActivePage.Layers.Item(measureLayerKey)
            End If

            Return result
        End Function

        ''' <summary>
        ''' 計測シェイプの取得
        ''' </summary>
        ''' <param name="measureShapeKey">計測シェイプのKey</param>
        ''' <returns>計測シェイプ（取得できなかったらNothing）</returns>
        Private Function GetMeasureShape(ByVal measureShapeKey As Integer) As SdoGroupShape
            Dim result As SdoGroupShape = Nothing

            ' A shape at the key counts only if it is a group shape carrying a MeasureShapeTag;
            ' any other shape stored under the same key returns Nothing.
            If _sdoActivePage.Shapes.Contains(measureShapeKey) Then
                Dim sdoShape = TryCast(_sdoActivePage.Shapes.Item(measureShapeKey), SdoGroupShape)
                If sdoShape IsNot Nothing AndAlso TypeOf sdoShape.Tag Is MeasureShapeTag Then
                    result = sdoShape
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' 計測シェイプを削除（が、元に戻せるようバッファリングを残す）
        ''' </summary>
        ''' <param name="undoBuffer">アンドゥバッファ</param>
        Private Sub DeleteMeasureShape(undoBuffer As SdoUndoBuffer)
            '計測シェイプを削除
            Dim remove As New SdoShapeKeyList
            ' Every shape with a MeasureShapeTag is collected regardless of its key, and the keys
            ' are gathered first so the Shapes collection is not altered while it is being walked.
            For Each shape In _sdoActivePage.Shapes
                If TypeOf shape.Tag Is MeasureShapeTag Then
                    remove.Add(shape.Key)
                End If
            Next
            For Each key In remove
                '元に戻る仕組みの中から削除
                undoBuffer.AddShape(SdoUndoActionTypes.Delete, key, True, False)
                _sdoActivePage.Shapes.Remove(key, True)
            Next

            '計測レイヤを削除
            Dim sdoLayer = Me.GetMeasureLayer(_measureLayerKey)
            If sdoLayer IsNot Nothing Then
                ' The measure layer is removed only when no shape still sits on it, meaning its
                ' key is absent from the per-layer counts or its count is 0; a layer that still
                ' holds other shapes stays.
                Dim countOfLayerKeys = _sdoActivePage.Shapes.GetCountOfLayerKeys()
                If Not countOfLayerKeys.ContainsKey(sdoLayer.Key) OrElse
                    countOfLayerKeys.Item(sdoLayer.Key) = 0 Then

                    '元に戻る仕組みの中から削除
                    undoBuffer.AddLayer(SdoUndoActionTypes.Delete, sdoLayer)
                    _sdoActivePage.Layers.Remove(sdoLayer)
                End If
            End If
        End Sub

        ''' <summary>
        ''' 計測レイヤを作成（復活）（無ければ作成）
        ''' </summary>
        ''' <param name="measureLayerKey">計測レイヤーのキー</param>
        ''' <param name="undoBuffer">アンドゥバッファ</param>
        Private Function RestoreMeasureLayer(
            measureLayerKey As Integer,
            undoBuffer As SdoUndoBuffer
        ) As Integer
            ' Lookup goes by key first, then by the measure layer name; a name match is kept only
            ' if its OwnerData is -1, the value this method writes when it creates the layer, so a
            ' user layer sharing the name is not taken over.
            Dim sdoLayer = Me.GetMeasureLayer(measureLayerKey)
            If sdoLayer Is Nothing Then
                'キーで見つからない場合⇒計測レイヤを名称検索
                sdoLayer = _sdoActivePage.Layers.ItemOfText(Constants.LayerNameOfMeasure)
                If sdoLayer IsNot Nothing Then
                    If sdoLayer.OwnerData <> -1 Then
                        'どうみてもユーザレイヤなら、作成時に生成する。
                        sdoLayer = Nothing
                    End If
                End If
            End If
            If sdoLayer Is Nothing Then
                'なければ作成
                sdoLayer = _sdoActivePage.Layers.Add(Constants.LayerNameOfMeasure)
                sdoLayer.GroupName = Constants.LayerNameOfMeasure
                sdoLayer.Visible = True
                sdoLayer.Background = False   '非背景レイヤとして作成
                sdoLayer.PointSearch = False
                sdoLayer.Printed = False
                sdoLayer.OwnerData = -1
                undoBuffer.AddLayer(SdoUndoActionTypes.Add, sdoLayer)
            End If
            ' A found but hidden layer is recorded as an undo Edit before it is shown, so the
            ' buffer holds its hidden state; the returned key is what RestoreMeasureShape needs to
            ' place a bar.
            If sdoLayer.Visible = False Then
                undoBuffer.AddLayer(SdoUndoActionTypes.Edit, sdoLayer)
                sdoLayer.Visible = True
            End If
            Return sdoLayer.Key
        End Function

        ''' <summary>
        ''' 計測シェイプを作成（復活）（無ければ作成）
        ''' </summary>
        ''' <param name="measureShapeKey">計測シェイプのKey</param>
        ''' <param name="measureLayerKey">計測レイヤーのKey</param>
        ''' <param name="objectTypeKey">オブジェクトタイプのKey</param>
        ''' <param name="undoBuffer">アンドゥバッファ</param>
        Private Function RestoreMeasureShape(
            measureShapeKey As Integer,
            measureLayerKey As Integer,
            objectTypeKey As ShapeLinkObjectTypeKeys,
            undoBuffer As SdoUndoBuffer
        ) As Integer

            ' ratio divides the paper world size by A1 height times 200, using the width for
            ' landscape and the height for portrait; a landscape page whose world width equals
            ' that product gives ratio 1, so the bar keeps its stencil thickness, and half that
            ' width gives 0.5.
            Dim paperSize As New SdoSize(_sdoActivePage.PaperWorldSize.Width, _sdoActivePage.PaperWorldSize.Height)
            '計測ラインを追加
            Dim ratio = If(_sdoActivePage.PaperOrientation = SdoPaperOrientations.Landscape,
                            _sdoActivePage.PaperWorldSize.Width / (SdoConstants.Papers(SdoPaperKeys.A1).Height * 200),
                            _sdoActivePage.PaperWorldSize.Height / (SdoConstants.Papers(SdoPaperKeys.A1).Height * 200))
            ' An existing bar is returned as it is, without resizing or moving; only a missing bar
            ' is copied from the stencil, so repeated calls do not pile up bars.
            Dim sdoShape = Me.GetMeasureShape(measureShapeKey)
            If sdoShape Is Nothing Then
                '無いなら追加
                Dim measureShapeDetail = FixedDatas.StencilShapes.GetFirstItemDetail(objectTypeKey)
                If measureShapeDetail IsNot Nothing Then
                    Dim cloneCollection = measureShapeDetail.CustomShape.GetScalingShapes(_sdoActivePage)
                    ' The stencil shapes are scaled for this page and copied onto the layer at
                    ' measureLayerKey, which must already exist; the topmost parent of the first
                    ' copy becomes the bar, and a result that is not a group shape leaves it
                    ' Nothing.
                    Dim sdoShapeList = _sdoActivePage.Shapes.AddShapesCopy(cloneCollection, _sdoActivePage.Layers(measureLayerKey))
                    sdoShape = TryCast(If(sdoShapeList.Count = 0, Nothing, sdoShapeList(0).TopMost()), SdoGroupShape)
                    If sdoShape IsNot Nothing Then
                        Dim shapeSize = New SdoSize()
                        Dim pinLocal = New SdoPoint()
                        Dim linkItem = objectTypeKey
                        ' The X bar is laid out 5000 long with its thickness scaled by ratio and
                        ' pinned at half the width and one sixth of the height, and the Y bar is
                        ' the transposed case; for paper 6000 by 4200 the X pin lands at (3000,
                        ' 700) and the Y pin at (1000, 2100).
                        If linkItem = ShapeLinkObjectTypeKeys.X計測バー Then
                            shapeSize.Width = 5000
                            shapeSize.Height = sdoShape.Height * ratio
                            pinLocal = New SdoPoint(paperSize.Width / 2, paperSize.Height / 6)
                        Else
                            shapeSize.Width = sdoShape.Width * ratio
                            shapeSize.Height = 5000
                            pinLocal = New SdoPoint(paperSize.Width / 6, paperSize.Height / 2)
                        End If
                        ' Resize works around the bar's current centre, and the pin is moved to
                        ' the computed point afterwards.
                        sdoShape.Resize(sdoShape.RectRegion.Center, shapeSize.Width, shapeSize.Height)
                        sdoShape.Pin = pinLocal
                        ' GetMeasureShape and DeleteMeasureShape recognise the bar by this tag;
                        ' the undo Add is recorded only after the bar is fully set up.
                        sdoShape.Tag = New MeasureShapeTag(objectTypeKey)
                        sdoShape.Refresh()
                        undoBuffer.AddShape(SdoUndoActionTypes.Add, sdoShape.Key, True, False)
                    End If
                End If
            End If

            ' -1 means no bar exists or could be made: no stencil detail for objectTypeKey,
            ' nothing copied, or a copy that is not a group shape.
            Return If(sdoShape Is Nothing, -1, sdoShape.Key)
        End Function

        ''' <summary>
        ''' 計測シェイプを指定位置に設置
        ''' </summary>
        ''' <param name="measureShapeKey">計測シェイプのキー</param>
        ''' <param name="measureShapeInfo">計測対象目のシェイプ情報</param>
        ''' <param name="undoBuffer">アンドゥバッファ</param>
        Private Sub SetMeasureShapePos(
            measureShapeKey As Integer,
            measureShapeInfo As BackgroundAdjustValue.MeasureShapeInfo,
            undoBuffer As SdoUndoBuffer
        )
            ' The shape at the key must already exist as a group shape, so a bar is restored
            ' before it is positioned; the edit is recorded in the undo buffer before any property
            ' changes.
            Dim sdoShape = TryCast(_sdoActivePage.Shapes.Item(measureShapeKey), SdoGroupShape)
            undoBuffer.AddShape(SdoUndoActionTypes.Edit, measureShapeKey, True, False)

            ' Pin type and pin are set first, then the size is applied around the new pin and the
            ' angle last, reproducing the geometry that RefreshBackgroundAdjustUI stored in
            ' MeasureShapeInfo.
            sdoShape.PinType = measureShapeInfo.PinType
            sdoShape.Pin = measureShapeInfo.Pin
            sdoShape.Resize(sdoShape.Pin, measureShapeInfo.Width, measureShapeInfo.Height)
            sdoShape.Angle = measureShapeInfo.Angle

            sdoShape.Refresh()
        End Sub

        ''' <summary>
        ''' 背景調整を実施する
        ''' </summary>
        ''' <param name="adjustValue">UI情報</param>
        ''' <param name="backgroundParentShapeKeys">背景シェイプ親のキー</param>
        ''' <param name="undoBuffer">アンドゥバッファ</param>
        ''' <returns>実行成功の場合True</returns>
        Private Function RunBackgroundAdjust(
            adjustValue As BackgroundAdjustValue,
            backgroundParentShapeKeys As SdoShapeKeyList,
            undoBuffer As SdoUndoBuffer,
            ByRef retException As Exception
        ) As Boolean
            '計算前に領域を飛び出すシェイプがあればエラーとする
            Dim result = False
            ' Runs in two passes so nothing changes unless every shape passes: first each
            ' background parent's scaled far corner is converted to a device point, and any
            ' exception from that conversion is returned through retException with a False result.
            retException = Nothing
            For Each backgroundParentShapeKey In backgroundParentShapeKeys
                Dim backgroundParentShape = Me._sdoActivePage.Shapes.Item(backgroundParentShapeKey)
                'ちょっとシェイプは変わるがキー指定で扱う
                Try
                    ' The probe point is X1 plus the scaled width and Y2 plus the scaled height;
                    ' X1 10, width 100 and WidthScale 2 give x 210, and Y2 50, height 40 and
                    ' HeightScale 0.5 give y 70.
                    Dim r = backgroundParentShape.RectRegion
                    Dim pointBase = New SdoPoint(r.X1 + r.Width * adjustValue.WidthScale,
                                                 r.Y2 + r.Height * adjustValue.HeightScale)
                    _sdoActivePage.ScreenDevice.GetDevicePoint((pointBase))
                Catch exception As Exception
                    retException = exception
                End Try
                ' The first failing shape ends the check, so later shapes are not probed and the
                ' undo buffer stays untouched.
                If retException IsNot Nothing Then Exit For
            Next
            If retException Is Nothing Then
                '飛び出さない⇒実施
                '再計算は於いといて、とりあえず変換させてみる
                For Each backgroundParentShapeKey In backgroundParentShapeKeys
                    ' Only after all shapes pass is each one recorded as an undo Edit and scaled
                    ' about the page origin (0, 0), so positions as well as sizes are multiplied
                    ' by the scales.
                    Dim backgroundParentShape = Me._sdoActivePage.Shapes.Item(backgroundParentShapeKey)
                    undoBuffer.AddShape(SdoUndoActionTypes.Edit, backgroundParentShapeKey, True)
                    backgroundParentShape.ChangeScale(New SdoPoint(0, 0), adjustValue.WidthScale, adjustValue.HeightScale)
                    backgroundParentShape.Refresh()
                Next

                result = True
            End If

            Return result
        End Function

        ''' <summary>
        ''' SDO用のSdoRootを生成
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function CreateSdoRoot(document As Document) As SdoRoot
            ' Shared, so a root can be built without a dialog instance; it turns on automatic
            ' image actions, line-tip connection, synced view location and keyboard shape moves,
            ' and sets the wheel zoom rate to 1.6.
            Dim sdoRoot = New Belnedex.DrawingObjects.SdoRoot With {
                .IsAutoImageAction = True,
                .IsAutoLineTipConnection = True,
                .MouseWheelZoomRate = 1.6,
                .IsSyncViewLocation = True,
                .IsKeybordActionShapeMove = True
            }
            Return sdoRoot
        End Function

        ''' <summary>
        ''' 初期化
        ''' </summary>
        Private Sub me_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            '回転処理属性を上書き
            _root.Commands.RotationCommand = New RotationShapesCommand(_root, _sdoActivePage, Nothing)

            ' Text macros use the .NET format "#,##0.0", which renders 1234.56 as "1,234.6".
            _sdoRoot.IsTextMacroFormat = "#,##0.0"

            'ウィンドウ最小サイズ（SDOダイアログ残り）
            Me.MinimumSize = New Drawing.Size()

            'FlexGridの初期化
            _flexGridInitialize = New FlexGridInitialize(_root, Me)
            ' The grid is registered with the shared initializer before its cells are laid out
            ' below.
            _flexGridInitialize.Regist(_backgroundAdjustGrid)

            'グリッドのフレームの調節。
            ' 全てのセル枠が表示されている。
            For i = 0 To _backgroundAdjustGrid.Cols.Fixed - 1
                ' Merging is allowed on every fixed column and fixed row so the label ranges below
                ' can span cells.
                _backgroundAdjustGrid.Cols(i).AllowMerging = True
            Next i

            For i = 0 To _backgroundAdjustGrid.Rows.Fixed - 1
                _backgroundAdjustGrid.Rows(i).AllowMerging = True
            Next i

            '図面の幅と計測幅の適用範囲を結合・テキスト設定
            Dim wRange = _backgroundAdjustGrid.GetCellRange(1, 0, 2, 1)
            ' Rows 1 to 2 hold width, rows 3 to 4 height and rows 5 to 6 scale, each labelled by a
            ' range over columns 0 to 1; the width and height labels get a second line with the
            ' unit [mm].
            wRange.Data = String.Concat(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート,
                34), ControlChars.CrLf, "[mm]")

            '図面の高さと計測高さの適用範囲を結合・テキスト設定
            Dim hRange = _backgroundAdjustGrid.GetCellRange(3, 0, 4, 1)
            hRange.Data = String.Concat(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート,
                35), ControlChars.CrLf, "[mm]")

            '倍率の適用範囲を結合・テキスト設定
            Dim scaleRange = _backgroundAdjustGrid.GetCellRange(5, 0, 6, 1)
            scaleRange.Data = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート,
                36)

            'ヘッダーのテキスト
            _backgroundAdjustGrid(1, 1) = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 37)
            ' Column 1 repeats the same two header texts for each row pair.
            _backgroundAdjustGrid(2, 1) = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 38)
            _backgroundAdjustGrid(3, 1) = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 37)
            _backgroundAdjustGrid(4, 1) = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 38)
            _backgroundAdjustGrid(5, 1) = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 37)
            _backgroundAdjustGrid(6, 1) = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 38)

            '行単位の編集可否
            _backgroundAdjustGrid.Rows(1).AllowEditing = False
            ' Only rows 3 and 4, the height pair, stay editable; the width and scale rows are
            ' locked.
            _backgroundAdjustGrid.Rows(2).AllowEditing = False
            _backgroundAdjustGrid.Rows(5).AllowEditing = False
            _backgroundAdjustGrid.Rows(6).AllowEditing = False

            'ヘッダーの背景色
            _backgroundAdjustGrid.Styles.Fixed.BackColor = SystemColors.Control

            'IMEモードと入力文字数制限を設定
            Dim eventTextBox = New TextBox()
            ' Column 2 edits go through a text box limited to 8 characters, and the IME is
            ' disabled for the grid.
            eventTextBox.MaxLength = 8
            _backgroundAdjustGrid.Cols(2).Editor = eventTextBox
            _backgroundAdjustGrid.ImeMode = ImeMode.Disable

            '編集できるセルのスタイル
            _editableCs = _backgroundAdjustGrid.Styles.Add("Editable")

            '編集できないセルのスタイル
            _notEditableCs = _backgroundAdjustGrid.Styles.Add("notEditable")
            _notEditableCs.BackColor = SystemColors.Control
            _notEditableCs.ForeColor = SystemColors.WindowText

            'すべてのセルの編集可否を設定
            Dim r As C1.Win.C1FlexGrid.CellRange

            ' 1行目 (1セル)
            r = _backgroundAdjustGrid.GetCellRange(1, 2, 2, 2)
            ' Column 2 styling mirrors the row editing flags: the width and scale pairs use the
            ' grey notEditable style, the height pair uses Editable.
            r.Style = _notEditableCs

            ' 2行目 (1セル)
            r = _backgroundAdjustGrid.GetCellRange(3, 2, 4, 2)
            r.Style = _editableCs

            ' 3行目 (1セル)
            r = _backgroundAdjustGrid.GetCellRange(5, 2, 6, 2)
            r.Style = _notEditableCs

            ' Row heights are fitted only after all texts, including the two-line labels, are in
            ' place.
            FlexGridInitialize.FitHeight(_backgroundAdjustGrid)
        End Sub

        ''' <summary>
        '''  プロパティを開く
        ''' </summary>
        ''' <param name="page"></param>
        ''' <param name="hitShape"></param>
        Private Sub ShowPropertyWindows(ByVal page As SdoPage, ByVal hitShape As SdoShape)
            ' Opens properties only through the shared shape property command, and only when that
            ' command is enabled.
            If _root.Commands.ShapeProperty.Enabled Then
                _root.Commands.ShapeProperty.Click()
            End If
        End Sub

        ''' <summary>
        ''' ルート
        ''' </summary>
        ''' <returns></returns>
        Private Function Get_root() As Root
            Return _root
        End Function

        ''' <summary>
        ''' 描画エリアの右クリックメニューを生成
        ''' </summary>
        ''' <param name="menuItem_Click"></param>
        ''' <param name="_root"></param>
        ''' <returns></returns>
        Private Function CreateDrawingPageMenu(
            menuItem_Click As EventHandler,
            ByVal _root As Root
        ) As ContextMenuStrip
            ' Each menu item carries its command object in Tag; adding the text "-" creates a
            ' separator, which has no Tag.
            Dim menu = New ContextMenuStrip()
            Dim menuItem As ToolStripMenuItem = Nothing

            '削除
            menuItem = New ToolStripMenuItem(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 39))
            menuItem.Tag = New DeleteCommand(_root, _sdoActivePage, _root.ImageManager.GetImage("address_switch"))
            menu.Items.Add(menuItem)
            '-
            menu.Items.Add("-")

            '左に回転
            Dim L90Command As CommandBase = New RotationL90Shapes(_root, _sdoActivePage, Lorvolin.Properties.Resources.toolbox_rotate_left)
            ' The quarter-turn commands supply their own caption text, while delete and free-angle
            ' rotation take their captions from the text resources.
            menuItem = New ToolStripMenuItem(L90Command.Text)
            menuItem.Tag = L90Command
            menu.Items.Add(menuItem)

            '右に回転
            Dim R90Command As CommandBase = New RotationR90Shapes(_root, _sdoActivePage, Lorvolin.Properties.Resources.toolbox_rotate_right)
            menuItem = New ToolStripMenuItem(R90Command.Text)
            menuItem.Tag = R90Command
            menu.Items.Add(menuItem)

            '角度指定で回転
            menuItem = New ToolStripMenuItem(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 40))
            menuItem.Tag = New RotationShapesCommand(_root, _sdoActivePage, Nothing)
            menu.Items.Add(menuItem)

            ' Command states are refreshed across all items before click handlers are attached,
            ' and only items with a Tag get a handler, so the separator is skipped.
            Dim items As List(Of ToolStripItem) = CommandBase.GetToolStripItems(menu)
            CommandBase.RefreshToolStripItems(items)

            'クリックイベント追加
            For Each item As ToolStripItem In items
                If item.Tag IsNot Nothing Then
                    AddHandler item.Click, AddressOf _menuItem_Click
                End If
            Next
            Return menu
        End Function


        ''' <summary>
        ''' SDOの初期化
        ''' </summary>
        Private Sub me_Shown(sender As Object, e As EventArgs) Handles Me.Shown
            ' The wait cursor covers all of the setup and is released at the end.
            _root.BeginWaitCursor()

            '右パレットの設定を読み込む
            Dim isAutoHiding As Boolean = _rightDockingTab.AutoHiding
            ' The saved dock width is applied only while the tab is not auto-hiding and only if
            ' positive; the auto-hide flag is read with the current state as its default.
            If isAutoHiding = False Then
                Dim w As Integer = _root.AppConfig.File.GetAttr(_controlConfigKeyName, _rightCommandDock.Name, "Width", _rightCommandDock.Width)
                If w > 0 Then
                    _rightCommandDock.Width = w
                End If
            End If
            _rightDockingTab.AutoHiding = _root.AppConfig.File.GetAttr(_controlConfigKeyName, _rightDockingTab.Name, "AutoHiding", isAutoHiding)

            'UIの初期化
            Me.RefreshUI()
            Me.Refresh()
            ' The UI is refreshed and painted before LoadPage, and AddHandlerOfSdo runs only
            ' afterwards, so the page's change handlers are not active while it loads.
            Me.LoadPage()

            '自動的にリンクされるハンドラを定義(ページの変更時にシェイプの状態を更新するハンドラを追加する)
            Me.AddHandlerOfSdo(_sdoActivePage)

            _root.EndWaitCursor()
        End Sub

        ''' <summary>
        ''' ダイアログのクローズ確認
        ''' </summary>
        Private Sub me_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
            ' The prompt appears only for a user close with unsaved page changes: Yes saves
            ' through UpdatePage, No discards through CancelPage, Cancel keeps the dialog open;
            ' closes for other reasons skip it.
            If e.CloseReason = CloseReason.UserClosing AndAlso _sdoActivePage.Saved = False Then
                Select Case MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 45), Me.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
                    Case DialogResult.Yes   '保存
                        Me.UpdatePage()
                    Case DialogResult.No    '変更を破棄
                        Me.CancelPage()
                    Case DialogResult.Cancel    'キャンセル
                        e.Cancel = True
                    Case Else
                End Select
            End If
        End Sub

        ''' <summary>
        ''' ダイアログの閉じる処理
        ''' </summary>
        Private Sub me_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
            '自動的にアンリンクされるハンドラを開放する(ページの変更時にシェイプの状態を更新するハンドラを削除する)
            Me.RemoveHandlerOfSdo(_sdoActivePage)

            ' Handlers were removed while the page still existed; the page and root are then
            ' disposed and their fields cleared.
            If _sdoActivePage IsNot Nothing Then
                _sdoActivePage.Dispose()
                _sdoActivePage = Nothing
            End If
            _sdoRoot.Dispose()
            _sdoRoot = Nothing

            ' The dock width is saved only when the tab is not auto-hiding, matching how me_Shown
            ' reads it, while the auto-hide flag is saved in every case.
            Dim isAutoHiding As Boolean = _rightDockingTab.AutoHiding
            If isAutoHiding = False Then
                _root.AppConfig.File.SetAttr(_controlConfigKeyName, _rightCommandDock.Name, "Width", _rightCommandDock.Width)
            End If
            _root.AppConfig.File.SetAttr(_controlConfigKeyName, _rightDockingTab.Name, "AutoHiding", isAutoHiding)

            ' Source page and document references are dropped and a full garbage collection is
            ' forced once the dialog is gone.
            _sourceSdoPage = Nothing
            _document = Nothing
            GC.Collect()
        End Sub

        ''' <summary>
        ''' キー入力受付（シェイプの削除を行う）
        ''' </summary>
        Private Sub me_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
            ' Only the Delete key is handled, and it is routed to the shared delete command only
            ' when that command is enabled.
            Dim keyCode = e.KeyCode
            Select Case keyCode
                Case Keys.Delete
                    '削除
                    If _root.Commands.Delete.Enabled Then
                        _root.Commands.Delete.Click()
                    End If
            End Select
        End Sub

    End Class

End Namespace
